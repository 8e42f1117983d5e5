' Exception type with no state of its own; its constructors forward message, inner exception or
' serialization data unchanged to Exception.
Imports System.Runtime.Serialization

<Serializable> Public Class PushDataException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)

        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)

        MyBase.New(message, innerException)
    End Sub
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        MyBase.New(info, context)
    End Sub
End Class
