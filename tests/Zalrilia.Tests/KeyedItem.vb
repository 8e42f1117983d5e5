Imports Zalrilia.Collections

''' <summary>
''' A caller's own item type: it carries its key and saves itself in the key/value format.
''' </summary>
Public Class KeyedItem
    Implements IKeyable(Of String), IKeyValuePairSerializable

    ''' <summary>
    ''' The key is kept in a private field so that it changes only through the constructor, Rename
    ''' or FromBytes.
    ''' </summary>
    Private _key As String
    Public Property Value As Integer

    ''' <summary>
    ''' The event is raised before the key changes. Handlers see the new key in the arguments while
    ''' Key still returns the old one.
    ''' </summary>
    Public Event KeyChanging(sender As Object, e As KeyChangingEventArgs(Of String)) Implements IKeyable(Of String).KeyChanging

    ''' <summary>
    ''' Leaves the key as Nothing and Value as 0 until FromBytes fills them in.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(key As String, value As Integer)
        _key = key
        Me.Value = value
    End Sub

    Public ReadOnly Property Key As String Implements IKeyable(Of String).Key
        Get
            Return _key
        End Get
    End Property

    Public Sub Rename(newKey As String)
        ' The event is raised before the assignment, so a keyed container can move the item while
        ' its old key is still readable.
        RaiseEvent KeyChanging(Me, New KeyChangingEventArgs(Of String)(newKey))
        _key = newKey
    End Sub

    ''' <summary>
    ''' The reader wraps the given bytes and is disposed once parsing ends.
    ''' </summary>
    Public Sub FromBytes(bytes() As Byte) Implements IKeyValuePairSerializable.FromBytes
        Using reader As New KeyValuePairReader(bytes)
            FromBytes(reader)
        End Using
    End Sub

    ''' <summary>
    ''' Reads fields until the stream ends or an "End" field appears. Unknown keys are skipped by
    ''' their size, so data with extra fields still loads. After "End" the loop stops, leaving any
    ''' following bytes in a shared reader for the caller.
    ''' </summary>
    Public Sub FromBytes(reader As KeyValuePairReader) Implements IKeyValuePairSerializable.FromBytes
        Do Until reader.EndOfStream
            Dim field As FieldKey = reader.ReadField()
            Select Case field.Key
                Case "Key" : _key = reader.ReadString(field.Size)
                Case "Val" : Value = reader.ReadInteger(field.Size)
                Case Else
                    reader.SkipBytes(field.Size)
                    If field.Key = "End" Then Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Serializes into a fresh writer and returns that writer's bytes.
    ''' </summary>
    Public Function ToBytes() As Byte() Implements IKeyValuePairSerializable.ToBytes
        Using writer As New KeyValuePairWriter()
            ToBytes(writer)
            Return writer.ToBytes()
        End Using
    End Function

    ''' <summary>
    ''' Writes the key, the value and an "End" marker whose value is 0. The push before and pop
    ''' after count only this item's bytes, even inside a shared writer, and the count is returned
    ''' as an Integer.
    ''' </summary>
    Public Function ToBytes(writer As KeyValuePairWriter) As Integer Implements IKeyValuePairSerializable.ToBytes
        writer.PushByteCounter()
        writer.Write("Key", _key)
        writer.Write("Val", Value)
        writer.Write("End", 0)
        Return CInt(writer.PopByteCounter())
    End Function

End Class

''' <summary>
''' An item keyed by a number, as the Integer-keyed selectable collections hold.
''' </summary>
Public Class NumberedItem
    Implements IKeyable(Of Integer)

    Public Event KeyChanging(sender As Object, e As KeyChangingEventArgs(Of Integer)) Implements IKeyable(Of Integer).KeyChanging

    Public Sub New(key As Integer)
        ' The key is fixed at construction and nothing in the class raises KeyChanging.
        Me.Key = key
    End Sub

    Public ReadOnly Property Key As Integer Implements IKeyable(Of Integer).Key

End Class
