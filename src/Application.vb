Imports System.Net
Imports Zalrilia.Security
Imports Zalrilia.ExceptionExt

Public Class Application

    ''' <summary>
    ''' Direct access to local IPv4 address.
    ''' </summary>
    ''' <value>[ready-only] IPv4 address.</value>
    ''' <returns>Current local IPv4 address.</returns>
    ''' <exception cref="IpAddressNotFoundException"></exception>
    Public Shared ReadOnly Property IpAddress As String
        Get
            For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

                Dim ipExt As System.Net.NetworkInformation.UnicastIPAddressInformationCollection = nic.GetIPProperties.UnicastAddresses

                For Each conn As System.Net.NetworkInformation.UnicastIPAddressInformation In ipExt
                    If conn.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork AndAlso Not Net.IPAddress.IsLoopback(conn.Address) Then
                        Return conn.Address.ToString
                    End If
                Next

            Next

            ' Reached only when no adapter has any IPv4 address other than loopback.
            Throw New IpAddressNotFoundException
        End Get
    End Property

    ''' <summary>
    ''' Direct access to 64-bit flag.
    ''' </summary>
    ''' <value>[ready-only] Flag indicating whether the program is being run on a 64-bit computer.</value>
    Public Shared ReadOnly Property Is64Bit As Boolean
        Get
            ' This reports the bitness of the process, not of Windows. A 32-bit process on
            ' 64-bit Windows gets False.
            Return Environment.Is64BitProcess
        End Get
    End Property

    ''' <summary>
    ''' Data directory where read/write data should be stored that is not fit into
    ''' a SQL database. The data directory used for the current computer account,
    ''' as all can see. Under XP this is something like:
    ''' c:\Documents and Settings\All Users
    ''' Under Vista/7 it is:
    ''' c:\ProgramData
    ''' </summary>
    ''' <returns>Data directory for the program.</returns>
    Public Shared Function DataDirectory() As String
        ' CurrentUserApplicationData ends in a company, product and version folder. Returning
        ' its Parent drops the version segment, so every version shares one folder.
        Dim identity As New System.IO.DirectoryInfo(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData)

        For Each drive As IO.DriveInfo In IO.DriveInfo.GetDrives
            ' Only a fixed drive is accepted. A network or removable root falls through to the
            ' folder under My Documents.
            If drive.DriveType = IO.DriveType.Fixed AndAlso drive.RootDirectory.Name = identity.Root.Name Then
                Return identity.Parent.FullName
            End If
        Next

        'If we couldn't determine this guy, let's send it back to the hell.
        Dim path As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Application Data")
        ' Only the fallback is created here. The primary path is returned as is.
        If Not (System.IO.Directory.Exists(path)) Then System.IO.Directory.CreateDirectory(path)
        Return path
    End Function

    ''' <summary>
    ''' Direct access to debug flag.
    ''' </summary>
    ''' <value>[ready-only] Flag indicating whether the program is being debugged.</value>
    Public Shared ReadOnly Property IsDebugging As Boolean
        Get
            Return System.Diagnostics.Debugger.IsAttached
        End Get
    End Property

    ''' <summary>
    ''' Get application-specific product name.
    ''' </summary>
    ''' <value>[readonly] String indicating the product name. This is set
    ''' as an assembly attribute and is defined in the project properties.</value>
    Protected Friend Shared ReadOnly Property ProductName As String
        Get
            Return My.Application.Info.ProductName
        End Get
    End Property

    ''' <summary>
    ''' Get application-specific product version.
    ''' </summary>
    ''' <value>[readonly] String indicating the product version. This is set
    ''' as an assembly attribute and is defined in the project properties.</value>
    Protected Friend Shared ReadOnly Property ProductVersion As String
        Get
            Return My.Application.Info.Version.ToString
        End Get
    End Property

    ''' <summary>
    ''' Shortcut for getting the program directory.
    ''' </summary>
    ''' <returns>String indicating the program directory.</returns>
    Public Shared Function ProgramDirectory() As String
        Return My.Application.Info.DirectoryPath
    End Function

    ''' <summary>
    ''' Copy files to the data directory (see <see cref="DataDirectory">DataDirectory</see>) if not
    ''' already exists or one with the same crytographic hash (see <see cref="CryptoTools.HashFile"></see>)
    ''' doesn't already exist.
    ''' </summary>
    ''' <param name="files">Array of files, where each file indicates the complete file path.</param>
    ''' <remarks>Program files must exist in the same directory as program.</remarks>
    ''' <param name="hashCheck">Flag to indicate whether or not to perform a hash check on all files. This
    ''' has a dramatic impact on performance on slower systems or with larger files, hence it is turned off
    ''' by default.</param>
    ''' <exception cref="ApplicationSyncDataDirectoryException"></exception>
    Public Shared Sub SyncDataDirectory(ByVal [file] As String)
        ' The single-file and no-flag overloads all end in the array overload with hashCheck
        ' False by default.
        Dim files(0) As String
        files(0) = [file]
        SyncDataDirectory(files, False)
    End Sub
    Public Shared Sub SyncDataDirectory(ByVal files As String())
        Call SyncDataDirectory(files, False)
    End Sub
    Public Shared Sub SyncDataDirectory(ByVal [file] As String, hashCheck As Boolean)
        Dim files(0) As String
        files(0) = [file]
        SyncDataDirectory(files, hashCheck)
    End Sub
    ''' <summary>
    ''' Names are relative. Each file is copied from the program directory to the same name
    ''' under the data directory. An existing copy is replaced only when hashCheck is set and
    ''' the hashes differ. The loop stops at the first failure, and files already copied stay in
    ''' place.
    ''' </summary>
    Public Shared Sub SyncDataDirectory(ByVal files As String(), hashCheck As Boolean)
        Dim readFile, writeFile, hash As String

        For index As Integer = 0 To files.Length - 1
            ' A name with subfolders needs those folders to exist under the data directory, or
            ' File.Copy throws.
            readFile = ProgramDirectory() + "\" + files(index)
            writeFile = DataDirectory() + "\" + files(index)

            If System.IO.File.Exists(readFile) Then
                hash = CryptoTools.HashFile(readFile)
                If Not System.IO.File.Exists(writeFile) OrElse (hashCheck AndAlso hash <> CryptoTools.HashFile(writeFile)) Then
                    ' Overwrite is required because a copy with a different hash is replaced.
                    System.IO.File.Copy(readFile, writeFile, True)
                    ' File.Copy carries the source attributes over. Resetting them to Archive
                    ' clears ReadOnly so a later sync can overwrite the file.
                    System.IO.File.SetAttributes(writeFile, System.IO.FileAttributes.Archive)

                    ' Rereading the attributes confirms that the reset and the copy both took
                    ' effect.
                    Dim attr As IO.FileAttributes = IO.File.GetAttributes(writeFile)
                    If (attr And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        Throw New ApplicationSyncDataDirectoryException("Could not remove read-only flag from " + writeFile + ".")
                    ElseIf Not System.IO.File.Exists(writeFile) Then
                        Throw New ApplicationSyncDataDirectoryException(readFile + " was not able to copy to " + writeFile)
                    End If
                End If
            Else
                ' A missing source file is an error, not a skip.
                Throw New ApplicationSyncDataDirectoryException("Read file " + readFile + " not found.")
            End If
        Next
    End Sub

End Class
