' Holds a one-dimensional array of Complex values and sends most arithmetic on it to native
' routines declared below through P/Invoke. Shared methods check that lengths match, allocate a
' result VectorComplex and let the native routine fill that result's array. The matching instance
' methods either take over the new array from the shared version or pass the held array to a
' native routine that changes it in place. Vectors are given to the native code as n-by-1 shapes:
' the length goes in the row argument and the constant 1 in the next. Limit queries, peak holding
' and byte conversion all read the same held array.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Mathematics
    <Serializable()> _
    Public Class VectorComplex
        Implements ICloneable, System.Collections.IEnumerable

#Region "   Declare API"

        ''' <summary>
        ''' The only state of the instance. Every member reads this array or replaces it, and binary
        ''' serialization of the class carries it.
        ''' </summary>
        Private _vector() As Complex

        ''' <summary>
        ''' Scalars are declared ByRef, so the native routines receive pointers to them. The result
        ''' goes into OutputMatrix, which the caller allocates at the full length before the call.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8add_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Add(<[In]()> ByVal AMatrix() As Complex, <[In]()> ByVal BMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef AlwaysOne As Integer, <Out()> ByVal OutputMatrix() As Complex)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8subtract_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Subtract(<[In]()> ByVal AMatrix() As Complex, <[In]()> ByVal BMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef AlwaysOne As Integer, <Out()> ByVal OutputMatrix() As Complex)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8multiply_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Multiply(<[In]()> ByVal AMatrix(,) As Complex, <[In]()> ByVal BMatrix() As Complex, ByRef NumberOfRowsA As Integer, ByRef NumberOfCross As Integer, ByRef AlwaysOne As Integer, <Out()> ByVal OutputMatrix() As Complex)
        End Sub

        ''' <summary>
        ''' Binds the same native entry point as _Multiply. Dot calls it with the shape 1 by n times
        ''' n by 1, so the output holds exactly one element.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8multiply_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Dot(<[In]()> ByVal AMatrix() As Complex, <[In]()> ByVal BMatrix() As Complex, ByRef AlwaysOne1 As Integer, ByRef NumberOfCross As Integer, ByRef AlwaysOne2 As Integer, <Out()> ByVal OutputMatrix() As Complex)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8multiplyterm_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _MultiplyTerm(<[In]()> ByVal AMatrix() As Complex, <[In]()> ByVal BMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef AlwaysOne As Integer, <Out()> ByVal OutputMatrix() As Complex)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8divideterm_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _DivideTerm(<[In]()> ByVal AMatrix() As Complex, <[In]()> ByVal BMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef AlwaysOne As Integer, <Out()> ByVal OutputMatrix() As Complex)
        End Sub

        ''' <summary>
        ''' Scale and Offset work in place. The array is marked In and Out so that the native
        ''' changes are marshaled back to the managed array.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8scale_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Scale(<[In](), Out()> ByVal AMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef AlwaysOne As Integer, ByRef ScaleFactor As Complex)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8offset_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Offset(<[In](), Out()> ByVal AMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef AlwaysOne As Integer, ByRef Offset As Complex)
        End Sub

        ''' <summary>
        ''' WhichOneFlag receives the integer value of a WhichOne member. MinValue and MaxValue are
        ''' written back through ByRef.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8minmax_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub MinMaxComplex(<[In]()> ByVal ComplexArray() As Complex, ByRef NumberOfSamples As Integer, ByRef MinValue As Single, ByRef MaxValue As Single, ByRef WhichOneFlag As Integer)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8conjugate_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _Conjugate(<[In](), Out()> ByVal AMatrix() As Complex, ByRef NumberOfRows As Integer, ByRef NumberOfColumns As Integer)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="computexps_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _ComputeXPS(<[In]()> ByVal Vector1() As Complex, <[In]()> ByVal Vector2() As Complex, ByRef NumberOfSamples As Integer, <Out()> ByVal XPSVector() As Complex)
        End Sub

        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="peakhold_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Sub _PeakHold(<[In](), Out()> ByVal Accumulate() As Complex, <[In]()> ByVal Vector() As Complex, ByRef NumberOfSamples As Integer)
        End Sub

        ''' <summary>
        ''' The sample range is passed by reference. Average gives it as 1 through Length.
        ''' </summary>
        <DllImport("ZalriliaUnmanagedMath.dll", EntryPoint:="c8average_", CallingConvention:=CallingConvention.Cdecl)> _
        Private Shared Function _Average(<[In]()> ByVal RealArray() As Complex, ByRef startSample As Integer, ByRef endSample As Integer) As Complex
        End Function

#End Region 'Declare API

#Region "   Properties"

        Public ReadOnly Property Contents() As Complex()
            Get
                ' Returns the held array itself, not a copy. Writing to its elements changes this
                ' vector, and a reference kept from here goes stale once an instance method
                ' replaces the array.
                Return _vector
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As Complex
            Get
                Return _vector(index)
            End Get
            Set(ByVal value As Complex)
                _vector(index) = value
            End Set
        End Property

        Public Property ItemOne(ByVal index As Integer) As Complex
            Get
                ' One-based access: ItemOne(1) reads element 0. ItemOne(0) or ItemOne(Length + 1)
                ' is out of range.
                Return _vector(index - 1)
            End Get
            Set(ByVal value As Complex)
                _vector(index - 1) = value
            End Set
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                ' An array that was never allocated counts as empty, so callers that only use
                ' Length see 0 instead of an exception.
                Return If(_vector Is Nothing, 0, _vector.Length)
            End Get
        End Property

#End Region 'Properties

#Region "   Constructors"

        Public Sub New(ByVal length As Integer)
            If (length < 0) Then
                Throw New ArgumentException("length must be 0 or greater.")
            Else
                ' Array.Resize on an unallocated array creates a new array of the requested size
                ' with default elements. A length of 0 therefore gives an empty array rather than
                ' Nothing.
                Array.Resize(_vector, length)
            End If
        End Sub

        ''' <param name="data">Is copied</param>
        Public Sub New(ByVal data() As Complex)
            ' The array is cloned, so this vector does not share the caller's array. Replacing an
            ' element in either one later does not affect the other.
            Me._vector = DirectCast(data.Clone(), Complex())
        End Sub

#End Region 'Constructors

#Region "   Arithmetic Functions"

        Public Sub Add(ByVal vector As VectorComplex)
            ' The shared Add builds a new array, and this instance adopts it. The old array is not
            ' changed, so a reference taken earlier from Contents keeps the old values.
            Me._vector = Add(Me, vector).Contents
        End Sub

        Public Shared Function Add(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            ' Only equal lengths are accepted. For example, lengths 4 and 5 throw here before any
            ' native call.
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A's length and B's length are not equal (Ai != Bi). They cannot be added (vectorA.Length = " & CStr(vectorA.Length) & ", vectorB.Length = " & CStr(vectorB.Length) & ").")
            End If
            Dim ResultVector As New VectorComplex(vectorA.Length)
            _Add(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, ResultVector.Contents)
            Return ResultVector
        End Function

        Public Shared Operator +(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            Return Add(vectorA, vectorB)
        End Operator

        Public Function Average() As Complex
            Return Average(Me)
        End Function

        Public Shared Function Average(ByVal vector As VectorComplex) As Complex
            ' The range starts at 1 and ends at Length, so a vector of 4 elements asks the native
            ' routine to average samples 1 through 4.
            Return _Average(vector.Contents, 1, vector.Length)
        End Function

        Public Sub Clear()
            ' Resets every element to its default value. The length stays the same.
            Array.Clear(_vector, 0, Length)
        End Sub

#End Region 'Arithmetic Functions

#Region "   Misc Functions"

        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        ''' <remarks>You can clone to a new instance of VectorComplex by using "Dim MyClone As VectorComplex = MyVectorComplexInstance.Clone()"</remarks>
        Public Function Clone() As VectorComplex
            ' An unallocated array clones to an empty vector. Otherwise the constructor copies the
            ' array, so the clone and the original change independently.
            If _vector Is Nothing Then
                Return New VectorComplex(0)
            Else
                Return New VectorComplex(_vector)
            End If
        End Function

        Public Sub Conjugate()
            ' The vector is described as Length rows by 1 column, and the conjugate is written
            ' back into the same array.
            _Conjugate(_vector, _vector.Length, 1)
        End Sub

        Public Sub Cross(ByVal vector As VectorComplex)
            Dim lengthA As Integer = _vector.Length
            Dim lengthB As Integer = vector.Length
            If lengthA <> lengthB Then Throw New ArgumentException("Length Mismatch.")

            ' The held array is passed both as an input and as the output, so the result replaces
            ' this vector's contents without a new allocation.
            _ComputeXPS(_vector, vector.Contents, lengthA, _vector)
        End Sub

        Public Shared Function Cross(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            Dim lengthA As Integer = vectorA.Length
            Dim lengthB As Integer = vectorB.Length
            If lengthA <> lengthB Then Throw New ArgumentException("Length Mismatch.")

            Dim ResultVector As New VectorComplex(lengthA)
            ' Unlike the instance Cross, both inputs stay unchanged. The result goes into a fresh
            ' vector of the shared length.
            _ComputeXPS(vectorA.Contents, vectorB.Contents, lengthA, ResultVector.Contents)

            Return ResultVector
        End Function

        Public Sub Divide(ByVal vector As VectorComplex)
            ' Element-by-element division through the shared Divide. This instance takes over the
            ' new result array.
            Me._vector = Divide(Me, vector)._vector
        End Sub

        Public Shared Function Divide(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A and B's length are not equal. They cannot be divided (vectorA.Length = " & CStr(vectorA.Length) & ", vectorB.Length = " & CStr(vectorB.Length) & ").")
            End If

            Dim ResultVector As New VectorComplex(vectorA.Length)
            _DivideTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, ResultVector.Contents)
            Return ResultVector
        End Function

        Public Shared Operator /(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            Return Divide(vectorA, vectorB)
        End Operator

        Public Function Dot(ByVal vector As VectorComplex) As Complex
            Return Dot(Me, vector)
        End Function

        Public Shared Function Dot(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As Complex
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A and B's length are not equal. They cannot be dotted (vectorA.Length = " & CStr(vectorA.Length) & ", vectorB.Length = " & CStr(vectorB.Length) & ").")
            End If

            Dim ResultVector(0) As Complex
            ' The product is computed as a 1 by n row times an n by 1 column. For length 3 the
            ' arguments are 1, 3, 1, and the single output element is the result.
            _Dot(vectorA.Contents, vectorB.Contents, 1, vectorA.Length, 1, ResultVector)
            Return ResultVector(0)
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Enumerates the held array directly, so the items come out in index order, one
            ' Complex each.
            Return _vector.GetEnumerator()
        End Function

        Public Function GetLimits(ByVal which As WhichOne) As Range
            Dim ResultRange As New Range
            ' On an empty vector the native routine is not called, and the Range comes back
            ' exactly as New created it.
            If Me.Length > 0 Then
                MinMaxComplex(Me.Contents, Me.Length, ResultRange.Low, ResultRange.High, which)
            End If
            Return ResultRange
        End Function

        Public Function GetIndividualLimits(ByVal startIndex As Integer, ByVal count As Integer, ByVal which As WhichOne) As Range
            ' All three checks run before any copying. For example, startIndex 2 with count 3 fits
            ' a vector of length 5, while startIndex 3 with count 3 throws.
            If startIndex < 0 Then Throw New System.ArgumentOutOfRangeException("The specified startIndex must be greater than or equal to 0.")
            If count < 0 Then Throw New System.ArgumentOutOfRangeException("The specified count must be greater than or equal to 0.")
            If startIndex + count > Length Then Throw New System.ArgumentOutOfRangeException("The specified startIndex and count are not within the boundaries of this VectorComplex. (startIndex=" & startIndex.ToString & ", count=" & count.ToString & ", VectorComplex Length=" & Length.ToString & ")")

            Dim ReturnVector As New VectorComplex(count)
            ' The requested slice is copied into a temporary vector, so the native min/max routine
            ' only sees those elements.
            Array.Copy(Contents, startIndex, ReturnVector.Contents, 0, ReturnVector.Length)

            Return ReturnVector.GetLimits(which)
        End Function

        Public Function GetLimits(ByVal startIndex As Integer, ByVal count As Integer) As DataLimits
            Dim ReturnLimits As New DataLimits
            ' No range checks are made here, so a bad startIndex or count surfaces as the
            ' exception thrown by Array.Copy.
            Dim ReturnVector As New VectorComplex(count)
            Array.Copy(Contents, startIndex, ReturnVector.Contents, 0, count)

            ' Four native passes over the same slice fill the limits. Real, Imaginary and Phase
            ' keep their full ranges, while only the High end of the magnitude range is kept.
            ReturnLimits.Real = ReturnVector.GetLimits(VectorComplex.WhichOne.Real)
            ReturnLimits.Imaginary = ReturnVector.GetLimits(VectorComplex.WhichOne.Imaginary)
            ReturnLimits.MagnitudeMaximum = ReturnVector.GetLimits(VectorComplex.WhichOne.Magnitude).High
            ReturnLimits.Phase = ReturnVector.GetLimits(VectorComplex.WhichOne.Phase)

            Return ReturnLimits
        End Function

        Public Enum WhichOne
            ''' <summary>
            ''' These integer values are passed unchanged to the native routine as its selection
            ''' flag.
            ''' </summary>
            Magnitude = 0
            Real = 1
            Imaginary = 2
            Phase = 3
        End Enum

        Public Sub Offset(ByVal value As Complex)
            ' Changes the held array in place, with no new allocation.
            _Offset(_vector, _vector.Length, 1, value)
        End Sub

        Public Shared Function Offset(ByVal vector As VectorComplex, ByVal value As Complex) As VectorComplex
            ' Copies the input first, so the native routine changes only the copy and the argument
            ' vector stays as it was.
            Dim ResultVector As New VectorComplex(vector.Contents)
            _Offset(ResultVector.Contents, vector.Length, 1, value)
            Return ResultVector
        End Function

        Public Sub Resize(ByVal length As Integer)
            ' A negative length is rejected before the held array is touched.
            If (length < 0) Then
                Throw New ArgumentException("length must be 0 or greater.")
            End If

            If _vector Is Nothing Then
                ReDim _vector(length)
            ElseIf length <> _vector.Length Then
                ' Array.Resize keeps the existing elements up to the new length and gives added
                ' elements their default value. When the length is unchanged, nothing is
                ' reallocated.
                Array.Resize(Me._vector, length)
            End If
        End Sub

#End Region 'Misc Functions

#Region "   Equalities"

        Public Sub Multiply(ByVal vector As VectorComplex)
            ' Multiplies element by element through the shared Multiply, then takes over its new
            ' array.
            Me._vector = Multiply(Me, vector)._vector
        End Sub

        Public Shared Function Multiply(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A and B's length are not equal. They cannot be multiplied (vectorA.Length = " & CStr(vectorA.Length) & ", vectorB.Length = " & CStr(vectorB.Length) & ").")
            End If

            Dim ResultVector As New VectorComplex(vectorA.Length)
            _MultiplyTerm(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, ResultVector.Contents)
            Return ResultVector
        End Function

        Public Shared Function Multiply(ByVal matrix As MatrixComplex, ByVal vector As VectorComplex) As VectorComplex
            ' The matrix column count must equal the vector length. For example, a 2 by 3 matrix
            ' needs a vector of length 3 and gives a result of length 2.
            If matrix.ColumnCount <> vector.Length Then
                Throw New ArgumentException("The matrix's column count and vectors's length are not equal. They cannot be multiplied (matrix.ColumnCount = " & CStr(matrix.ColumnCount) & ", vector.Length = " & CStr(vector.Length) & ").")
            End If

            Dim ResultVector As New VectorComplex(matrix.RowCount)
            ' The matrix row count, the shared dimension and 1 describe a RowCount by ColumnCount
            ' matrix times a ColumnCount by 1 column.
            _Multiply(matrix.Contents, vector.Contents, matrix.RowCount, matrix.ColumnCount, 1, ResultVector.Contents)
            Return ResultVector
        End Function

        ''' <summary>
        ''' The * operator on two vectors multiplies element by element. It does not take a dot
        ''' product; Dot returns that.
        ''' </summary>
        Public Shared Operator *(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            Return Multiply(vectorA, vectorB)
        End Operator

        Public Shared Operator *(ByVal matrix As MatrixComplex, ByVal vector As VectorComplex) As VectorComplex
            Return Multiply(matrix, vector)
        End Operator

        Public Sub Scale(ByVal value As Complex)
            ' Multiplies every element by value in place.
            _Scale(_vector, _vector.Length, 1, value)
        End Sub

        ''' <summary>
        ''' Although this is an instance method, it reads only its arguments. It returns a scaled
        ''' copy and leaves both the argument vector and this instance unchanged.
        ''' </summary>
        Public Function Scale(ByVal vector As VectorComplex, ByVal value As Complex) As VectorComplex
            Dim Rows As Integer = vector.Length
            Dim ResultVector As New VectorComplex(vector.Contents)
            _Scale(ResultVector.Contents, Rows, 1, value)
            Return ResultVector
        End Function

        Public Sub Subtract(ByVal vector As VectorComplex)
            ' Subtracts through the shared Subtract, then takes over the new array it returns.
            Me._vector = Subtract(Me, vector).Contents
        End Sub

        Public Shared Function Subtract(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            If vectorA.Length <> vectorB.Length Then
                Throw New ArgumentException("Vector A's length and B's length are not equal (Ai != Bi). They cannot be subracted (vectorA.Length = " & CStr(vectorA.Length) & ", vectorB.Length = " & CStr(vectorB.Length) & ").")
            End If
            Dim ResultVector As New VectorComplex(vectorA.Length)
            _Subtract(vectorA.Contents, vectorB.Contents, vectorA.Length, 1, ResultVector.Contents)
            Return ResultVector
        End Function

        Public Shared Operator -(ByVal vectorA As VectorComplex, ByVal vectorB As VectorComplex) As VectorComplex
            Return Subtract(vectorA, vectorB)
        End Operator

#End Region 'Equalities

#Region "   Non-Math"

        Public Sub PeakHold(ByVal vector As VectorComplex)
            Dim lengthA As Integer = Me._vector.Length
            Dim lengthB As Integer = vector.Length
            If lengthA <> lengthB Then Throw New ArgumentException("Length Mismatch.")

            For r As Integer = 0 To Me._vector.Length - 1
                ' An element is replaced only when the incoming magnitude squared is strictly
                ' larger. For example, an existing 3+4i (25) is kept over an incoming 0+5i (also
                ' 25).
                If vector(r).MagnitudeSquared() > _vector(r).MagnitudeSquared() Then
                    _vector(r) = vector(r)
                End If
            Next r
        End Sub

#End Region 'Non-Math

#Region "   Serialization"

        Public Shared Function FromBytes(ByVal value() As Byte) As VectorComplex
            'convert the byte array to a vector
            Dim myStream As New MemoryStream(value)
            Dim myBinaryReader As New BinaryReader(myStream)
            Try

                ' Integer division drops any trailing partial element. For example, 20 bytes give
                ' 2 elements, and the last 4 bytes are never read.
                Dim Rows As Integer = CInt(myStream.Length \ 8) 'each number is 8 bytes (4 for real, 4 for imaginary)
                Dim vector As New VectorComplex(Rows)
                For h As Integer = 0 To Rows - 1
                    ' BinaryReader reads little-endian Singles, the real part first and then the
                    ' imaginary part, matching the order ToBytes writes.
                    vector.Contents(h).Real = myBinaryReader.ReadSingle
                    vector.Contents(h).Imaginary = myBinaryReader.ReadSingle
                Next h
                Return vector

            Finally
                ' Runs on success and on a read failure alike, so both the stream and the reader
                ' are closed before the method leaves.
                myStream.Close()
                myBinaryReader.Close()
            End Try
        End Function

        Public Function ToBytes(ByVal count As Integer) As Byte()
            'convert the vector to a byte array
            Dim myStream As New MemoryStream
            Dim myBinaryWriter As New BinaryWriter(myStream)
            Try

                ' A count at least as large as the vector pads the output, and a smaller count
                ' truncates it. For example, length 3 with count 5 gives 3 written elements plus 2
                ' zero elements, while count 2 writes only the first 2 elements.
                If count >= Me.Contents.Length Then
                    'write vectorcomplex (size = length*4bytes for reals, and length*4bytes for imaginaries)
                    For J As Integer = 0 To Me.Contents.Length - 1
                        myBinaryWriter.Write(Me.Contents(J).Real)
                        myBinaryWriter.Write(Me.Contents(J).Imaginary)
                    Next J

                    'write the rest of the bytes as zeros
                    For J As Integer = Me.Contents.Length To count - 1
                        ' Each padding element is two Single zeros, so it reads back as 0 + 0i in
                        ' FromBytes.
                        myBinaryWriter.Write(0.0F)
                        myBinaryWriter.Write(0.0F)
                    Next J
                Else
                    For J As Integer = 0 To count - 1
                        myBinaryWriter.Write(Me.Contents(J).Real)
                        myBinaryWriter.Write(Me.Contents(J).Imaginary)
                    Next J
                End If

                ' ToArray copies the written bytes out before the Finally block closes the stream.
                Return myStream.ToArray

            Finally
                myStream.Close()
                myBinaryWriter.Close()
            End Try
        End Function

        Public Function ToBytes() As Byte()
            ' Passing Length writes every element once, 8 bytes each, with no zero padding. An
            ' empty vector gives an empty array.
            Return ToBytes(Me.Contents.Length)
        End Function

#End Region

    End Class
End Namespace
