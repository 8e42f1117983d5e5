''' <summary>
''' A field name paired with the byte length of its value, as returned by
''' KeyValuePairReader.ReadField.
''' </summary>
Public Structure FieldKey
    Private _key As String
    Private _size As Integer
    ''' <summary>
    ''' Gets the key of the key / value pair.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property
    ''' <summary>
    ''' Gets the size in bytes of the key / value pair.
    ''' </summary>
    Public ReadOnly Property Size As Integer
        Get
            Return _size
        End Get
    End Property

    Public Sub New(ByVal key As String, ByVal size As Integer)
        _key = key
        _size = size
    End Sub
End Structure
