Public Class PushData
    Public Enum Type
        Image
        Audio
    End Enum

    ''' <summary>
    ''' The getter ignores the type and always returns the clipboard image. The setter accepts
    ''' only Image and throws PushDataException for any other type.
    ''' </summary>
    Default Public Property [Clipboard](ByVal type As PushData.Type) As Object
        Get
            'Return the image from the clipboard.
            Return My.Computer.Clipboard.GetImage
        End Get
        Set(ByVal value As Object)
            'Set the clipboard item with the specified type to the specified value.
            Select Case type
                Case PushData.Type.Image
                    My.Computer.Clipboard.SetImage(DirectCast(value, System.Drawing.Image))

                Case Else
                    Throw New PushDataException(CInt(type) & " is not recognized as a valid PushData.Type.")
            End Select
        End Set
    End Property
End Class
