Imports System.Text

Namespace SystemInfo

    ''' <summary>
    ''' Exposes a fixed set of Win32_OperatingSystem properties as labelled text lines.
    ''' </summary>
    Public Class OperatingSystem

        ''' <summary>
        ''' Property names, in the order that both the query and the dump use them.
        ''' </summary>
        Private _rowKeys As String()
        Private _rowValues As String()

        Public Sub New()
            _rowKeys = New String() {"Manufacturer", "CSName", "Caption", "TotalVisibleMemorySize", "FreePhysicalMemory", "TotalVirtualMemorySize", "FreeVirtualMemory", "ServicePackMajorVersion", "Version"}
            ' Values are read once here, so TextDump reports this snapshot and not current
            ' figures.
            _rowValues = Query.WmiQuery("Win32_OperatingSystem", _rowKeys)
        End Sub

        Public Function TextDump() As String
            Dim sb As New StringBuilder()
            ' Keys and values are read by the same index, so _rowValues must hold at least one
            ' entry per key, in matching order, or the indexing throws.
            For i As Integer = 0 To _rowKeys.Length - 1
                sb.AppendLine("OperatingSystem_" & _rowKeys(i) & ": " & _rowValues(i))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
