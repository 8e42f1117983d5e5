''' <summary>
''' An object that saves itself to and loads itself from the key/value byte format of
''' KeyValuePairWriter and KeyValuePairReader.
''' </summary>
Public Interface IKeyValuePairSerializable

    ''' <summary>
    ''' Loads the object from a whole byte array.
    ''' </summary>
    Sub FromBytes(ByVal bytes() As Byte)

    ''' <summary>
    ''' Loads the object from the reader's current position, leaving the reader after its fields.
    ''' </summary>
    Sub FromBytes(ByVal reader As KeyValuePairReader)

    ''' <summary>
    ''' Saves the object to a new byte array.
    ''' </summary>
    Function ToBytes() As Byte()

    ''' <summary>
    ''' Appends the object to the writer and returns the number of bytes appended, which
    ''' KeyValuePairWriter uses to go back and fill the field header.
    ''' </summary>
    Function ToBytes(ByVal writer As KeyValuePairWriter) As Integer

End Interface
