Imports System.IO
Imports System.Net.NetworkInformation

Public Class ApplicationTests

    <Fact>
    Public Sub AnswersForThisMachineAndProcess()
        ' This gathers the non-loopback IPv4 addresses of every interface. IpAddress is checked
        ' only when the machine has one, so a machine without a network still passes.
        Dim addresses = NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(nic) nic.GetIPProperties().UnicastAddresses).
            Where(Function(a) a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(a.Address)).
            Select(Function(a) a.Address.ToString())
        If addresses.Any() Then Assert.Contains(Zalrilia.Application.IpAddress, addresses)
        Assert.Equal(IntPtr.Size = 8, Zalrilia.Application.Is64Bit)
        Assert.Equal(Debugger.IsAttached, Zalrilia.Application.IsDebugging)
        Assert.True(Directory.Exists(Zalrilia.Application.DataDirectory()))
        Assert.True(Directory.Exists(Zalrilia.Application.ProgramDirectory()))
    End Sub

    <Fact>
    Public Sub SyncDataDirectoryCopiesAndReplacesOnlyWithHashCheck()
        ' A fresh GUID in the name keeps this run from colliding with files left by earlier runs.
        Dim name As String = "sync" & Guid.NewGuid().ToString("N") & ".txt"
        Dim source As String = Path.Combine(Zalrilia.Application.ProgramDirectory(), name)
        Dim copy As String = Path.Combine(Zalrilia.Application.DataDirectory(), name)
        Try
            File.WriteAllText(source, "one")
            ' The source is made read-only so the test can check that the copy does not inherit
            ' that attribute.
            File.SetAttributes(source, FileAttributes.ReadOnly)
            Zalrilia.Application.SyncDataDirectory(name)
            Assert.Equal("one", File.ReadAllText(copy))
            Assert.Equal(0, CInt(File.GetAttributes(copy) And FileAttributes.ReadOnly))

            File.SetAttributes(source, FileAttributes.Normal)
            File.WriteAllText(source, "two")
            ' Without the second argument, a changed source leaves the existing copy alone.
            ' Passing True makes the copy take the new contents.
            Zalrilia.Application.SyncDataDirectory(name)
            Assert.Equal("one", File.ReadAllText(copy))
            Zalrilia.Application.SyncDataDirectory(name, True)
            Assert.Equal("two", File.ReadAllText(copy))

            ' A name with no matching file in the program directory must throw this exception.
            Assert.Throws(Of ApplicationSyncDataDirectoryException)(Sub() Zalrilia.Application.SyncDataDirectory("missing" & name))
        Finally
            File.Delete(source)
            File.Delete(copy)
        End Try
    End Sub

End Class
