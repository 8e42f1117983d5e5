Imports System.IO
Imports Zalrilia.SystemInfo

Public Class SystemInfoTests

    ''' <summary>
    ''' Returns the trimmed text after the first colon on the first line that starts with key, so
    ''' "MemTotal:  16384 kB" gives "16384 kB"; First throws if no line matches.
    ''' </summary>
    Private Shared Function _MachineValue(file As String, key As String) As String
        Dim line As String = IO.File.ReadLines(file).First(Function(l) l.StartsWith(key))
        Return line.Substring(line.IndexOf(":"c) + 1).Trim()
    End Function

    <Fact>
    Public Sub DumpsListEveryKeyWithThisMachinesValues()
        ' Keeps only the number before the unit, which is the kilobyte count the dumps must echo.
        Dim memoryKilobytes As String = _MachineValue("/proc/meminfo", "MemTotal").Split(" "c)(0)

        Dim os As String = New SystemInfo.OperatingSystem().TextDump()
        ' Each dump line reads "Class_Key: value" plus a newline; including the newline stops a
        ' longer value from matching by its prefix.
        Assert.Contains("OperatingSystem_CSName: " & Net.Dns.GetHostName() & Environment.NewLine, os)
        Assert.Contains("OperatingSystem_TotalVisibleMemorySize: " & memoryKilobytes & Environment.NewLine, os)
        Assert.Contains("OperatingSystem_Version: " & File.ReadAllText("/proc/sys/kernel/osrelease").Trim() & Environment.NewLine, os)
        Assert.Contains("OperatingSystem_Manufacturer: n/a", os)

        Dim processor As String = New Processor().TextDump()
        Assert.Contains("Processor_Name: " & _MachineValue("/proc/cpuinfo", "model name") & Environment.NewLine, processor)
        ' The processor dump must hold exactly seven non-empty lines.
        Assert.Equal(7, processor.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Length)

        Dim video As String() = New Video().TextDump().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' The video dump must hold twelve non-empty lines, each of them prefixed "Video_".
        Assert.Equal(12, video.Length)
        Assert.All(video, Sub(line) Assert.StartsWith("Video_", line))

        Dim memory As New MemoryUsage()
        ' GetValue(0) is the total in kilobytes and must equal MemTotal; GetValue(1) is only
        ' checked for being positive.
        Assert.Equal(CInt(memoryKilobytes), memory.GetValue(0))
        Assert.True(memory.GetValue(1) > 0)
        Assert.StartsWith("TotalVisibleMemorySize = " & memoryKilobytes & "  FreePhysicalMemory = ", memory.TextDump())
    End Sub

    <Fact>
    Public Sub SoftwareAndFileVersionsAreGiven()
        Assert.Matches("^\d+\.\d+\.\d+$", New Software().DotNetVersion)
        Assert.StartsWith("1.0.0", Query.FileVersion(GetType(Zalrilia.Memory)))
    End Sub

    <Fact>
    Public Sub NetworkListsThisComputer()
        ' Computers gives an untyped collection, so Cast(Of String) is needed before Contains can
        ' compare host names.
        Assert.Contains(Net.Dns.GetHostName(), New Network().Computers().Cast(Of String)())
    End Sub

End Class
