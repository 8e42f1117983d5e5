' Lists the names of machines announced on the network by calling the Windows NetServerEnum API at
' information level 100, asking for workstations and servers together. The API allocates one
' buffer of consecutive SERVER_INFO_100 records. Computers walks that buffer by structure size,
' copies each name into an ArrayList, and frees the buffer with NetApiBufferFree. A nonzero return
' code gives an empty list.
Imports System.Runtime.InteropServices

Namespace SystemInfo

    Public Class Network

        Private Declare Unicode Function NetServerEnum Lib "netapi32" (ByVal servername As IntPtr, ByVal level As Integer, ByRef bufferPtr As IntPtr, ByVal prefMaxLen As Integer, ByRef entriesRead As Integer, ByRef totalEntries As Integer, ByVal serverType As Integer, ByVal domain As IntPtr, ByVal resumeHandle As IntPtr) As Integer

        Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" (ByVal buffer As IntPtr) As Long

        Public Function Computers() As ArrayList
            Dim bufPtr As IntPtr
            Dim entriesRead As Integer
            Dim list As New ArrayList()
            Dim resumeHandle, structSize, serverTypeServer As Integer
            Dim serverTypeWorkstation As Integer = 1
            serverTypeServer = 2
            bufPtr = IntPtr.Zero
            Dim tmpBuffer As IntPtr = IntPtr.Zero
            entriesRead = 0
            Dim totalEntries As Integer = 0
            resumeHandle = 0
            structSize = Marshal.SizeOf(GetType(SERVER_INFO_100))
            Dim ret, i As Integer
            Dim serverInfo As SERVER_INFO_100
            Dim nullPtr As IntPtr
            Try
                ' nullPtr is never assigned, so it is IntPtr.Zero, meaning no server or domain
                ' filter; a prefMaxLen of -1 lets the API allocate as much as it needs.
                ret = NetServerEnum(nullPtr, 100, bufPtr, -1, entriesRead, totalEntries, serverTypeWorkstation Or serverTypeServer, nullPtr, New IntPtr(resumeHandle))
                If ret = 0 Then
                    For i = 0 To entriesRead - 1
                        ' Records are packed back to back, so the third record starts at bufPtr +
                        ' 2 * structSize.
                        tmpBuffer = New IntPtr(bufPtr.ToInt64() + i * structSize)
                        serverInfo = DirectCast(Marshal.PtrToStructure(tmpBuffer, GetType(SERVER_INFO_100)), SERVER_INFO_100)
                        list.Add(serverInfo.sv100_name)
                    Next
                End If
            Finally
                NetApiBufferFree(bufPtr)
            End Try
            Return list
        End Function

        ''' <summary>
        ''' Sequential layout that matches the native record: the platform id, then a pointer to a
        ''' Unicode name, which is marshaled into a String.
        ''' </summary>
        Private Structure SERVER_INFO_100
            Friend sv100_platform_id As Integer
            <MarshalAs(UnmanagedType.LPWStr)>
            Friend sv100_name As String
        End Structure

    End Class

End Namespace
