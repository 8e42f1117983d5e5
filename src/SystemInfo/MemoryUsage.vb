' Reads four memory counters from the WMI class Win32_OperatingSystem once, at construction, into
' two parallel arrays that share the same index. TextDump and PrintValue format these as key =
' value text, and GetValue returns one value as a number. No later call refreshes the snapshot.
Namespace SystemInfo

    Public Class MemoryUsage

        Private _rowKeys As String()
        Private _rowValues As String()

        Public Sub New()
            _rowKeys = New String() {"TotalVisibleMemorySize", "FreePhysicalMemory", "TotalVirtualMemorySize", "FreeVirtualMemory"}
            _rowValues = Query.WmiQuery("Win32_OperatingSystem", _rowKeys)
        End Sub

        Public Function TextDump() As String
            Dim result As String = String.Empty
            For i As Integer = 0 To _rowKeys.Length - 1
                result = result & PrintValue(i) & "  "
            Next
            Return result
        End Function

        Public Function PrintValue(ValueIndex As Integer) As String
            If ValueIndex < _rowKeys.Length Then
                Return _rowKeys(ValueIndex) & " = " & _rowValues(ValueIndex)
            End If
            Return String.Empty
        End Function

        Public Function GetValue(ValueIndex As Integer) As Integer
            If ValueIndex < _rowValues.Length Then
                ' Val reads the leading number and gives 0 for n/a, the text that Query stores
                ' when a property is missing.
                Return CInt(Val(_rowValues(ValueIndex)))
            End If
            Return 0
        End Function

    End Class

End Namespace
