Imports System.Text

Namespace SystemInfo

    ''' <summary>
    ''' Reports selected Win32_VideoController properties as labelled text lines.
    ''' </summary>
    Public Class Video

        Private _rowKeys As String()
        Private _rowValues As String()

        Public Sub New()
            ' Twelve property names, so the dump emits twelve lines, one per name, in this order.
            _rowKeys = New String() {"AdapterCompatibility", "AdapterRAM", "CurrentBitsPerPixel", "DriverDate", "DriverVersion", "InstalledDisplayDrivers", "Name", "Status", "VideoArchitecture", "VideoMemoryType", "VideoModeDescription", "VideoProcessor"}
            ' With several video controllers, the values of the last instance overwrite those of
            ' earlier ones.
            _rowValues = Query.WmiQuery("Win32_VideoController", _rowKeys)
        End Sub

        Public Function TextDump() As String
            Dim sb As New StringBuilder()
            ' Output is built only from the arrays filled by the constructor, so repeated calls
            ' return the same text.
            For i As Integer = 0 To _rowKeys.Length - 1
                ' The "Video_" prefix sets these lines apart from the OperatingSystem_ and
                ' Processor_ lines.
                sb.AppendLine("Video_" & _rowKeys(i) & ": " & _rowValues(i))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
