Imports System.Text

Namespace SystemInfo

    ''' <summary>
    ''' Reports selected Win32_Processor properties as labelled text lines.
    ''' </summary>
    Public Class Processor

        Private _rowKeys As String()
        Private _rowValues As String()

        Public Sub New()
            ' The name at position i of this list labels the value at position i of _rowValues.
            _rowKeys = New String() {"Name", "Family", "OtherFamilyDescription", "Caption", "Description", "NumberOfCores", "Status"}
            ' When several processors are reported, WmiQuery keeps the values of the last
            ' instance.
            _rowValues = Query.WmiQuery("Win32_Processor", _rowKeys)
        End Sub

        Public Function TextDump() As String
            Dim sb As New StringBuilder()
            For i As Integer = 0 To _rowKeys.Length - 1
                ' Each key becomes one line, such as "Processor_Status: " followed by its value.
                sb.AppendLine("Processor_" & _rowKeys(i) & ": " & _rowValues(i))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
