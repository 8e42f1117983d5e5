' Writes typed values into an in-memory byte stream as fields, each an 8-byte header (a 4-byte
' space-padded name and an Int32 payload size) followed by the payload. The Write overloads all go
' through _WriteField for the header and then write the value with a BinaryWriter using Unicode
' encoding. For dictionaries and IKeyValuePairSerializable objects the payload size is unknown up
' front. For those, a "TEMP" header is written first, the bytes written after it are measured, and
' the header is then rewritten in place. ToBytes returns everything written so far.
Imports System.Drawing

''' <summary>
''' Writes data to a format that may be deserialized from a SQL CE data table.
''' </summary>
''' <remarks></remarks>
Public Class KeyValuePairWriter
    Implements IDisposable

    Private _writer As IO.BinaryWriter
    ''' <summary>
    ''' Holds the stream lengths recorded by PushByteCounter, so nested counts are measured
    ''' innermost first.
    ''' </summary>
    Private _byteCounts As Stack(Of Long)
    Private _disposedValue As Boolean

#Region "  Constructor  "

    ''' <summary>
    ''' Creates a new Writer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        _writer = New IO.BinaryWriter(New IO.MemoryStream, System.Text.Encoding.Unicode)
        _byteCounts = New Stack(Of Long)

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
                _writer.Close()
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

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

#End Region

#Region "  Methods  "

    ''' <summary>
    ''' Pushes a new byte counter to the stack.  The longest byte counter
    ''' is called whenever WriteField is called.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PushByteCounter()

        _byteCounts.Push(_writer.BaseStream.Length)

    End Sub

    ''' <summary>
    ''' Pops the longest byte counter length from the stack.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PopByteCounter() As Long

        If _byteCounts.Count = 0 Then Throw New InvalidOperationException("No byte counters exist.  You must call PushByteCounter to begin counting bytes.")

        ' Gives the bytes written since the matching push, e.g. a push at length 100 and a pop at
        ' length 160 returns 60.
        Return _writer.BaseStream.Length - _byteCounts.Pop

    End Function

    Public Function ToBytes() As Byte()

        ' ToArray copies the whole stream whatever the current Position is.
        Dim memoryStream As System.IO.MemoryStream = CType(_writer.BaseStream, System.IO.MemoryStream)
        Return memoryStream.ToArray

    End Function

    Public Sub Write(ByVal fieldName As String, ByVal value As Boolean)

        _WriteField(fieldName, 1)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Double)

        _WriteField(fieldName, 8)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Color)

        _WriteField(fieldName, 4)
        _writer.Write(value.ToArgb)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Byte)

        _WriteField(fieldName, 1)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Short)

        _WriteField(fieldName, 2)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Single)

        _WriteField(fieldName, 4)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Integer)

        _WriteField(fieldName, 4)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As String)

        ' A null or empty value writes nothing at all, not even the header, so no field of this
        ' name appears in the output.
        If String.IsNullOrEmpty(value) = True Then Return

        ' With Unicode encoding each Char takes two bytes, so "abc" is declared as 6 bytes.
        _WriteField(fieldName, value.Length * 2)
        For Each c As Char In value
            _writer.Write(c)
        Next

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value() As Byte)

        If value Is Nothing Then Throw New ArgumentNullException("value cannot be null.")

        _WriteField(fieldName, value.Length)
        _writer.Write(value)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As DateTime)

        _WriteField(fieldName, 8)
        _writer.Write(value.ToBinary)

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal value As Guid)

        ' Stored as text through the String overload, so the 36-character form is written as 72
        ' bytes.
        Write(fieldName, value.ToString())

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal values As Dictionary(Of Integer, Single))

        ' Placeholder header of 8 bytes that is overwritten once the payload size is known.
        _WriteField("TEMP", 0)

        Dim tempCount As Integer

        'Write the key-value pairs that define this dictionary
        PushByteCounter()
        For Each kvp As KeyValuePair(Of Integer, Single) In values
            Write("Key", kvp.Key)
            Write("Val", kvp.Value)
        Next
        ' The "End" field marks the end of the pairs for a reader.
        Write("End", 0)
        tempCount = CInt(PopByteCounter)

        ' The 8 covers the placeholder's name and size. For example, two pairs (12 bytes per
        ' field) plus End give 60 bytes, so this seeks back 68 bytes.
        _writer.BaseStream.Position -= tempCount + 8
        _WriteField(fieldName, tempCount)
        ' Returns to the end of the payload so that later writes append instead of overwriting it.
        _writer.BaseStream.Position += tempCount

    End Sub

    Public Sub Write(ByVal fieldName As String, ByVal serializeableObject As IKeyValuePairSerializable)

        'Write a temp key
        _WriteField("TEMP", 0)

        'Serialize to this write without otherwise changing the stream
        Dim tempCount As Integer = serializeableObject.ToBytes(Me)

        'Write our key at the temp's location
        _writer.BaseStream.Position -= tempCount + 8
        ' The patched size is whatever ToBytes returned, so that count must equal the bytes it
        ' wrote after the placeholder.
        _WriteField(fieldName, tempCount)
        _writer.BaseStream.Position += tempCount

    End Sub

    Private Sub _WriteField(ByVal fieldName As String, ByVal size As Integer)

        If String.IsNullOrEmpty(fieldName) = True _
            OrElse fieldName.Length > 4 _
        Then Throw New ArgumentException("fieldName must be set to a string containing 1 to 4 characters.")

        ' Pads short names, e.g. "Key" becomes "Key ", so that exactly four bytes are written.
        fieldName &= "    "
        For i As Integer = 0 To 3
            _writer.Write(CByte(Asc(fieldName.Chars(i))))
        Next

        ' The size is written as a 4-byte Int32, which completes the 8-byte header.
        _writer.Write(size)

    End Sub

#End Region

End Class
