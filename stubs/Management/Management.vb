' Stand-in for the WMI query classes of System.Management, which have no WMI behind them under
' Mono. Only what Zalrilia.SystemInfo.Query calls. It answers "SELECT <names or *> FROM <class>"
' from this machine's own files for the classes that the SystemInfo classes query:
' Win32_OperatingSystem (/etc/os-release, /proc/sys/kernel/osrelease, /proc/meminfo),
' Win32_Processor (/proc/cpuinfo) and Win32_VideoController (/sys/class/drm). A property the
' machine cannot tell is present with no value; an unknown class gives no rows.
Namespace System.Management

    ''' <summary>
    ''' The text of a query.
    ''' </summary>
    Public Class ObjectQuery

        Private _queryString As String

        Public Sub New(ByVal queryString As String)
            _queryString = queryString
        End Sub

        Friend ReadOnly Property QueryString As String
            Get
                Return _queryString
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Runs a query against this machine.
    ''' </summary>
    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private _query As ObjectQuery

        Public Sub New(ByVal query As ObjectQuery)
            _query = query
        End Sub

        ''' <summary>
        ''' One object per instance of the queried class, holding the selected properties.
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim match As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(_query.QueryString, "^\s*SELECT\s+(.+?)\s+FROM\s+(\w+)\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' A query that does not match this SELECT … FROM pattern throws ArgumentException in
            ' this stub, whereas System.Management reports an invalid query with a
            ' ManagementException.
            If Not match.Success Then Throw New ArgumentException("Not a query of the form SELECT ... FROM class: " & _query.QueryString)

            Dim names As String() = Nothing
            If match.Groups(1).Value.Trim <> "*" Then names = match.Groups(1).Value.Split(","c).Select(Function(n) n.Trim).ToArray()

            Dim result As New ManagementObjectCollection
            For Each instance As Dictionary(Of String, Object) In MachineClasses.Instances(match.Groups(2).Value)
                Dim properties As New List(Of PropertyData)
                For Each pair In instance
                    ' A selected name that the class lacks is dropped without complaint here,
                    ' whereas WMI rejects such a query as invalid.
                    If names Is Nothing OrElse names.Contains(pair.Key, StringComparer.OrdinalIgnoreCase) Then properties.Add(New PropertyData(pair.Key, pair.Value))
                Next
                result.Add(New ManagementObject(properties))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Dispose does nothing in this stub, whereas the System.Management searcher releases its
        ''' WMI resources when disposed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>
    ''' The objects that a query returned.
    ''' </summary>
    Public Class ManagementObjectCollection
        Implements IEnumerable

        Private _items As New List(Of ManagementObject)

        Friend Sub Add(ByVal item As ManagementObject)
            _items.Add(item)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' One instance of a class, with its properties.
    ''' </summary>
    Public Class ManagementObject
        Implements IDisposable

        Private _properties As PropertyDataCollection

        Friend Sub New(ByVal properties As List(Of PropertyData))
            _properties = New PropertyDataCollection(properties)
        End Sub

        Public ReadOnly Property Properties As PropertyDataCollection
            Get
                Return _properties
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>
    ''' The properties of one object, in the class's order.
    ''' </summary>
    Public Class PropertyDataCollection
        Implements IEnumerable

        ''' <summary>
        ''' This stub's collection can only be enumerated, whereas System.Management's
        ''' PropertyDataCollection can also be indexed by property name and has a Count.
        ''' </summary>
        Private _items As List(Of PropertyData)

        Friend Sub New(ByVal items As List(Of PropertyData))
            _items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' A property's name and value; the value is Nothing when the machine cannot tell it.
    ''' </summary>
    Public Class PropertyData

        Private _name As String
        Private _value As Object

        Friend Sub New(ByVal name As String, ByVal value As Object)
            _name = name
            _value = value
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Reads the classes' instances from this machine.
    ''' </summary>
    Friend Module MachineClasses

        Friend Function Instances(ByVal className As String) As List(Of Dictionary(Of String, Object))
            Select Case className.ToLowerInvariant()
                Case "win32_operatingsystem"
                    Return New List(Of Dictionary(Of String, Object)) From {_OperatingSystem()}
                Case "win32_processor"
                    Return _Processors()
                Case "win32_videocontroller"
                    Return _VideoControllers()
                Case Else
                    Return New List(Of Dictionary(Of String, Object))
            End Select
        End Function

        Private Function _OperatingSystem() As Dictionary(Of String, Object)
            Dim release As Dictionary(Of String, String) = _ReadPairs("/etc/os-release", "="c)
            Dim memory As Dictionary(Of String, String) = _ReadPairs("/proc/meminfo", ":"c)
            Dim kilobytes = Function(key As String) As Long
                                If Not memory.ContainsKey(key) Then Return 0
                                Return CLng(memory(key).Split(" "c)(0))
                            End Function
            Dim available As Long = kilobytes("MemAvailable")

            Dim result As New Dictionary(Of String, Object)
            result("Manufacturer") = Nothing
            result("CSName") = Net.Dns.GetHostName()
            result("Caption") = If(release.ContainsKey("PRETTY_NAME"), release("PRETTY_NAME").Trim(""""c), Nothing)
            ' Memory sizes are boxed as Long in this stub, whereas WMI returns these properties as
            ' UInt64.
            result("TotalVisibleMemorySize") = If(memory.ContainsKey("MemTotal"), CObj(kilobytes("MemTotal")), Nothing)
            result("FreePhysicalMemory") = If(memory.ContainsKey("MemAvailable"), CObj(available), Nothing)
            result("TotalVirtualMemorySize") = If(memory.ContainsKey("MemTotal"), CObj(kilobytes("MemTotal") + kilobytes("SwapTotal")), Nothing)
            result("FreeVirtualMemory") = If(memory.ContainsKey("MemAvailable"), CObj(available + kilobytes("SwapFree")), Nothing)
            result("ServicePackMajorVersion") = Nothing
            result("Version") = _ReadLine("/proc/sys/kernel/osrelease")
            Return result
        End Function

        ''' <summary>
        ''' One instance per physical processor package listed in /proc/cpuinfo.
        ''' </summary>
        Private Function _Processors() As List(Of Dictionary(Of String, Object))
            Dim result As New List(Of Dictionary(Of String, Object))
            If Not IO.File.Exists("/proc/cpuinfo") Then Return result

            Dim seen As New List(Of String)
            For Each block As String In IO.File.ReadAllText("/proc/cpuinfo").Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim cpu As Dictionary(Of String, String) = _ParsePairs(block.Split(CChar(vbLf)), ":"c)
                Dim package As String = If(cpu.ContainsKey("physical id"), cpu("physical id"), "0")
                If seen.Contains(package) Then Continue For
                seen.Add(package)

                Dim caption As String = Nothing
                If cpu.ContainsKey("cpu family") AndAlso cpu.ContainsKey("model") AndAlso cpu.ContainsKey("stepping") Then
                    caption = If(cpu.ContainsKey("vendor_id"), cpu("vendor_id") & " ", "") & "Family " & cpu("cpu family") & " Model " & cpu("model") & " Stepping " & cpu("stepping")
                End If

                Dim instance As New Dictionary(Of String, Object)
                instance("Name") = If(cpu.ContainsKey("model name"), cpu("model name"), Nothing)
                ' Family and NumberOfCores hold the raw text from /proc/cpuinfo in this stub,
                ' whereas WMI returns both as unsigned integers.
                instance("Family") = If(cpu.ContainsKey("cpu family"), cpu("cpu family"), Nothing)
                instance("OtherFamilyDescription") = Nothing
                instance("Caption") = caption
                instance("Description") = caption
                instance("NumberOfCores") = If(cpu.ContainsKey("cpu cores"), cpu("cpu cores"), Nothing)
                instance("Status") = Nothing
                result.Add(instance)
            Next
            Return result
        End Function

        ''' <summary>
        ''' One instance per display device (cardN) under /sys/class/drm.
        ''' </summary>
        Private Function _VideoControllers() As List(Of Dictionary(Of String, Object))
            Dim result As New List(Of Dictionary(Of String, Object))
            Const DRM As String = "/sys/class/drm"
            If Not IO.Directory.Exists(DRM) Then Return result

            For Each card As String In IO.Directory.GetFileSystemEntries(DRM).Where(Function(p) Text.RegularExpressions.Regex.IsMatch(IO.Path.GetFileName(p), "^card\d+$")).OrderBy(Function(p) p)
                Dim device As Dictionary(Of String, String) = _ReadPairs(IO.Path.Combine(card, "device", "uevent"), "="c)
                Dim driver As String = If(device.ContainsKey("DRIVER"), device("DRIVER"), Nothing)

                Dim mode As String = Nothing
                For Each connector As String In IO.Directory.GetFileSystemEntries(DRM, IO.Path.GetFileName(card) & "-*")
                    If mode Is Nothing Then mode = _ReadLine(IO.Path.Combine(connector, "modes"))
                Next

                Dim instance As New Dictionary(Of String, Object)
                instance("AdapterCompatibility") = _ReadLine(IO.Path.Combine(card, "device", "vendor"))
                instance("AdapterRAM") = Nothing
                ' CurrentBitsPerPixel holds the text read from the file in this stub, whereas WMI
                ' returns it as an unsigned integer.
                instance("CurrentBitsPerPixel") = _ReadLine("/sys/class/graphics/fb0/bits_per_pixel")
                instance("DriverDate") = Nothing
                instance("DriverVersion") = If(driver Is Nothing, Nothing, _ReadLine("/sys/module/" & driver & "/version"))
                instance("InstalledDisplayDrivers") = driver
                instance("Name") = IO.Path.GetFileName(card) & If(driver Is Nothing, "", " (" & driver & ")")
                instance("Status") = _ReadLine(IO.Path.Combine(card, "device", "power_state"))
                instance("VideoArchitecture") = Nothing
                instance("VideoMemoryType") = Nothing
                instance("VideoModeDescription") = mode
                instance("VideoProcessor") = _ReadLine(IO.Path.Combine(card, "device", "device"))
                result.Add(instance)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The first line of a file, or Nothing when it is missing or empty.
        ''' </summary>
        Private Function _ReadLine(ByVal path As String) As String
            Try
                If Not IO.File.Exists(path) Then Return Nothing
                Dim line As String = IO.File.ReadLines(path).FirstOrDefault()
                If String.IsNullOrWhiteSpace(line) Then Return Nothing
                Return line.Trim()
            Catch ex As IO.IOException
                Return Nothing
            Catch ex As UnauthorizedAccessException
                Return Nothing
            End Try
        End Function

        Private Function _ReadPairs(ByVal path As String, ByVal separator As Char) As Dictionary(Of String, String)
            If Not IO.File.Exists(path) Then Return New Dictionary(Of String, String)
            Return _ParsePairs(IO.File.ReadAllLines(path), separator)
        End Function

        ''' <summary>
        ''' "key separator value" lines; the first of a repeated key wins.
        ''' </summary>
        Private Function _ParsePairs(ByVal lines As String(), ByVal separator As Char) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            For Each line As String In lines
                Dim at As Integer = line.IndexOf(separator)
                If at <= 0 Then Continue For
                Dim key As String = line.Substring(0, at).Trim()
                If Not result.ContainsKey(key) Then result(key) = line.Substring(at + 1).Trim()
            Next
            Return result
        End Function

    End Module

End Namespace
