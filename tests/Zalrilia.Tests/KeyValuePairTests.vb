Imports System.Drawing

Public Class KeyValuePairTests

    ''' <summary>
    ''' Reads the next field header, checks its key, and returns its size. The typed Read call takes
    ''' that size to know how many bytes belong to the value.
    ''' </summary>
    Private Shared Function _Field(reader As KeyValuePairReader, key As String) As Integer
        Dim field As FieldKey = reader.ReadField()
        Assert.Equal(key, field.Key)
        Return field.Size
    End Function

    <Fact>
    Public Sub EveryWriteOverloadReadsBack()
        ' DateTime equality compares ticks, so reading the value back must keep DateTime.Now to
        ' full tick precision.
        Dim stamp As DateTime = DateTime.Now
        Dim id As Guid = Guid.NewGuid()
        Dim bytes As Byte()
        Using writer As New KeyValuePairWriter()
            writer.Write("Bool", True)
            writer.Write("Byte", CByte(200))
            writer.Write("Shrt", CShort(-3))
            writer.Write("Int", 123456)
            writer.Write("Sngl", 1.25F)
            writer.Write("Dbl", 2.5)
            writer.Write("Colr", Color.FromArgb(10, 20, 30, 40))
            writer.Write("Str", "text")
            writer.Write("Byts", New Byte() {1, 2, 3})
            writer.Write("Date", stamp)
            writer.Write("Guid", id)
            writer.Write("Dict", New Dictionary(Of Integer, Single) From {{1, 1.5F}, {2, -2.5F}})
            ' The bytes are taken inside the Using block, before the writer is disposed.
            bytes = writer.ToBytes()
        End Using

        ' Fields are read in the order they were written. Each typed read must consume exactly its
        ' own field, or every later header would be misread.
        Using reader As New KeyValuePairReader(bytes)
            Assert.True(reader.ReadBoolean(_Field(reader, "Bool")))
            Assert.Equal(CByte(200), reader.ReadByte(_Field(reader, "Byte")))
            Assert.Equal(CShort(-3), reader.ReadShort(_Field(reader, "Shrt")))
            Assert.Equal(123456, reader.ReadInteger(_Field(reader, "Int")))
            Assert.Equal(1.25F, reader.ReadSingle(_Field(reader, "Sngl")))
            Assert.Equal(2.5, reader.ReadDouble(_Field(reader, "Dbl")))
            ' The colours are compared through ToArgb, because Color equality also compares name
            ' and known-colour state, not only the ARGB value.
            Assert.Equal(Color.FromArgb(10, 20, 30, 40).ToArgb(), reader.ReadColor(_Field(reader, "Colr")).ToArgb())
            Assert.Equal("text", reader.ReadString(_Field(reader, "Str")))
            Assert.Equal(New Byte() {1, 2, 3}, reader.ReadBytes(_Field(reader, "Byts")))
            Assert.Equal(stamp, reader.ReadDateTime(_Field(reader, "Date")))
            Assert.Equal(id, reader.ReadGUID(_Field(reader, "Guid")))
            Dim values As Dictionary(Of Integer, Single) = reader.ReadDictionary(_Field(reader, "Dict"))
            Assert.Equal(1.5F, values(1))
            Assert.Equal(-2.5F, values(2))
            ' After the last field the reader must be at the end of the stream, so nothing written
            ' was left unread.
            Assert.True(reader.EndOfStream)
        End Using
    End Sub

    <Fact>
    Public Sub FieldOfOtherSizeIsSkippedAndStreamStaysAligned()
        Dim bytes As Byte()
        Using writer As New KeyValuePairWriter()
            ' "Val" holds a Short, but the reader is asked for an Integer. The size mismatch
            ' yields 0 and the field's bytes are skipped, so "Next" is still found in place and
            ' reads 7.
            writer.Write("Val", CShort(5))
            writer.Write("Next", 7)
            bytes = writer.ToBytes()
        End Using

        Using reader As New KeyValuePairReader(bytes)
            Assert.Equal(0, reader.ReadInteger(_Field(reader, "Val")))
            Assert.Equal(7, reader.ReadInteger(_Field(reader, "Next")))
        End Using
    End Sub

    <Fact>
    Public Sub ByteCounterCountsBytesBetweenPushAndPop()
        Using writer As New KeyValuePairWriter()
            writer.Write("Skip", 1)
            ' Counting starts at the push, so "Skip" is not included. The 24 bytes returned by the
            ' pop cover only the headers and values of fields A and B.
            writer.PushByteCounter()
            writer.Write("A", 1)
            writer.Write("B", "xy")
            Assert.Equal(24L, writer.PopByteCounter())
        End Using
    End Sub

End Class
