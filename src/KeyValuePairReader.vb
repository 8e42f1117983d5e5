Imports System.Drawing

''' <summary>
''' Reads the formatted data that is contained within a SQL CE data table.
''' </summary>
''' <remarks></remarks>
Public Class KeyValuePairReader
    Implements IDisposable

    Private _disposedValue As Boolean
    Private _reader As System.IO.BinaryReader


#Region "  Constructor  "

    ''' <summary>
    ''' The bytes are read with Unicode encoding, so each ReadChar consumes two bytes, which matches
    ''' how KeyValuePairWriter writes characters.
    ''' </summary>
    Public Sub New(ByVal bytes() As Byte)

        If bytes Is Nothing Then
            Throw New ArgumentNullException("bytes cannot be null.")
        End If

        'Create the reader
        _reader = New System.IO.BinaryReader(New System.IO.MemoryStream(bytes), System.Text.Encoding.Unicode)

    End Sub

#End Region

#Region "  IDisposable  "

    ''' <summary>
    ''' Releases unmanaged resources.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposedValue Then
            If disposing Then
                _reader.Close()
            End If
        End If
        Me._disposedValue = True
    End Sub

    ''' <summary>
    ''' Releases all resources.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "  Properties  "

    Public ReadOnly Property EndOfStream() As Boolean
        Get
            Return _reader.BaseStream.Length = _reader.BaseStream.Position
        End Get
    End Property

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the current Position as a percentage of the total Length of the byteset.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PositionPercentage() As Single
        Get
            If _reader.BaseStream.Length = 0 Then Return 0

            ' The result is a fraction, not a percent: at position 50 of 200 bytes it returns
            ' 0.25.
            Return _reader.BaseStream.Position / _reader.BaseStream.Length
        End Get
    End Property

#End Region

#Region "  Methods  "

    ''' <summary>
    ''' Every typed read takes the size stored in the field header. If that size differs from the
    ''' type's width, the bytes are skipped and the type's default value is returned, so a field
    ''' whose stored size changed does not misalign the rest of the stream.
    ''' </summary>
    Public Function ReadBoolean(ByVal byteCount As Integer) As Boolean

        If byteCount = 1 Then
            Return _reader.ReadBoolean()
        Else
            'Make sure we skip the appropriate number of bytes if 
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    Public Function ReadBytes(ByVal byteCount As Integer) As Byte()
        Return _reader.ReadBytes(byteCount)
    End Function

    Public Function ReadByte(ByVal byteCount As Integer) As Byte

        If byteCount = 1 Then
            Return _reader.ReadByte()
        Else
            'Make sure we skip the appropriate number of bytes if 
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    ''' <summary>
    ''' Only the ARGB value is stored, so a named color comes back as an unnamed color with the same
    ''' components.
    ''' </summary>
    Public Function ReadColor(ByVal byteCount As Integer) As Color
        If byteCount = 4 Then
            Return Color.FromArgb(ReadInteger(byteCount))
        Else
            'Make sure we skip the appropriate number of bytes if 
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    Public Function ReadDouble(ByVal byteCount As Integer) As Double

        If byteCount = 8 Then
            Return _reader.ReadDouble()
        Else
            'Make sure we skip the appropriate number of bytes if
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    ''' <summary>
    ''' Reads the next field and returns the key and byteCount.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadField() As FieldKey

        ' Every field starts with an 8-byte header: four single-byte name characters, space
        ' padded, then an Int32 size. Trimming strips the padding, so "Val " is read as "Val".
        Dim key As String = String.Empty
        For i As Integer = 0 To 3
            key = key & Chr(_reader.ReadByte)
        Next

        Return New FieldKey(key.Trim, _reader.ReadInt32)


    End Function

    Public Function ReadInteger(ByVal byteCount As Integer) As Int32

        If byteCount = 4 Then
            Return _reader.ReadInt32()
        Else
            'Make sure we skip the appropriate number of bytes if 
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    Public Function ReadShort(ByVal byteCount As Integer) As Int16

        If byteCount = 2 Then
            Return _reader.ReadInt16()
        Else
            'Make sure we skip the appropriate number of bytes if 
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    Public Function ReadSingle(ByVal byteCount As Integer) As Single

        If byteCount = 4 Then
            Return _reader.ReadSingle()
        Else
            'Make sure we skip the appropriate number of bytes if 
            'the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    Public Function ReadString(ByVal byteCount As Integer) As String

        Dim result As String = String.Empty
        ' Two bytes per character: a size of 8 reads 4 characters, and a size of 0 reads none and
        ' returns an empty string.
        For i As Integer = 0 To CInt(byteCount / 2 - 1)
            result &= _reader.ReadChar()

        Next

        Return result

    End Function

    Public Function ReadDateTime(ByVal byteCount As Integer) As DateTime

        If byteCount = 8 Then
            Dim binaryData As Long = _reader.ReadInt64
            Return Date.FromBinary(binaryData)
        Else
            'Make sure we skip the appropriate number of bytes if the data byteCount has changed.
            SkipBytes(byteCount)
        End If
    End Function

    ''' <summary>
    ''' Reads Key/Val field pairs until an "End" field or the end of the stream. A repeated key
    ''' makes Dictionary.Add throw ArgumentException.
    ''' </summary>
    Public Function ReadDictionary(ByVal byteCount As Integer) As Dictionary(Of Integer, Single)

        'Build a list of values
        Dim values As New Dictionary(Of Integer, Single)

        'Read the values
        Do While EndOfStream = False

            'Read the Key
            Dim keyField As FieldKey = ReadField()

            'Check for the end of this dictionary
            If keyField.Key = "End" Then
                ' The End marker carries an Int32 payload, which must be consumed so the next
                ' field starts at the right place.
                SkipBytes(keyField.Size)
                Return values
            End If

            'Read the Key value
            Dim keyValue As Integer = ReadInteger(keyField.Size)

            'Read the Value key
            Dim valueField As FieldKey = ReadField()

            'Read the Value
            Dim valueValue As Single = ReadSingle(valueField.Size)

            values.Add(keyValue, valueValue)

        Loop

        Return values

    End Function

    Public Function ReadGUID(ByVal byteCount As Integer) As Guid

        Dim stringValue As String = ReadString(byteCount)
        ' The field holds the GUID's text form, and the Guid constructor throws FormatException
        ' for anything else.
        Return New System.Guid(stringValue)

    End Function

    ''' <summary>
    ''' Used to seek forward in the stream and skip unneeded bytes.
    ''' </summary>
    ''' <param name="byteCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SkipBytes(ByVal byteCount As Integer) As Integer

        ' Returns the new absolute position, not the count skipped. Seeking past the end does not
        ' throw here; the next read does.
        Return _reader.BaseStream.Seek(byteCount, IO.SeekOrigin.Current)

    End Function

#End Region

End Class
