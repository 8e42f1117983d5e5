' Records the runtime version once, at construction. It is exposed both as DotNetVersion and as
' the single key/value row that TextDump prints, one line per row, with a Software_ prefix.
Imports System.Text

Namespace SystemInfo

    Public Class Software

        Private _rowKeys As String()
        Private _rowValues As String()
        Private _dotNetVersion As String

        Public ReadOnly Property DotNetVersion As String
            Get
                Return _dotNetVersion
            End Get
        End Property

        Public Sub New()
            ' Joins Major, Minor and Revision and leaves out Build, so Major 1, Minor 2, Build 3,
            ' Revision 4 gives 1.2.4.
            _dotNetVersion = CStr(Environment.Version.Major) & "." & CStr(Environment.Version.Minor) & "." & CStr(Environment.Version.Revision)
            _rowKeys = New String() {"DotNetVersion"}
            _rowValues = New String() {_dotNetVersion}
        End Sub

        Public Function TextDump() As String
            Dim sb As New StringBuilder()
            For i As Integer = 0 To _rowKeys.Length - 1
                sb.AppendLine("Software_" & _rowKeys(i) & ": " & _rowValues(i))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
